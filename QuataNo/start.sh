#!/bin/bash
# QuataNo の起動: 必要ならビルドし、初期テーブルをデータフォルダに入れてから実行する。
#   ./start.sh            (X の画面がなければ xvfb-run の仮想画面で動く)
set -e
here=$(cd "$(dirname "$0")" && pwd)
src="$here/src"
bin="$src/bin/Debug/net48"

# ビルド（実行ファイルがないか、ソースの方が新しいとき）
if [ ! -f "$bin/QuataNo.exe" ] || [ -n "$(find "$src" "$here/../FlatCombo/src" "$here/../DataGrid205/src" \
     -path '*/obj' -prune -o -path '*/bin' -prune -o \
     \( -name '*.vb' -o -name '*.resx' -o -name '*.vbproj' \) -newer "$bin/QuataNo.exe" -print -quit)" ]; then
  (cd "$src" && dotnet build -nologo -v q)
fi

# データフォルダ（$HOME/205/<ProgramName>）の初期テーブル。名前はプログラムから取る
name=$(sed -n 's/.*Const ProgramName As String = "\(.*\)".*/\1/p' "$src/mdlMain.vb")
root="$HOME/205/$name"
for t in TbInit TbBankInit; do
  if [ ! -d "$root/$t" ]; then
    mkdir -p "$root"
    cp -r "$here/$t" "$root/$t"
  fi
done

export LANG=ja_JP.UTF-8 LC_ALL=ja_JP.UTF-8 MONO_IOMAP=all
cd "$bin"
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono QuataNo.exe "$@"
else
  exec mono QuataNo.exe "$@"
fi
