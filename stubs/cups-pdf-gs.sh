#!/bin/sh
# Part of the stand-in printer (see cups-pdf-printer.sh, which installs this as cups-pdf's
# "GhostScript"). cairo, which Mono prints through, gives every subset of a font the same
# /FontName; Ghostscript's pdfwrite then merges the subsets and turns clashing glyphs into
# Type 3 glyphs without text, so pdftotext loses characters of the printout. This numbers the
# FontNames of the PostScript job, then runs gs with the same arguments.
for last; do :; done
tmp=$(mktemp) || exit 1
awk '/^\/FontName \/[^ ]+ def$/ { n++; sub(/ def$/, "_" n " def") } { print }' "$last" > "$tmp"
n=$#; i=0
for a; do
    i=$((i + 1))
    [ $i -lt $n ] && set -- "$@" "$a"
done
shift $n
/usr/bin/gs "$@" "$tmp"
rc=$?
rm -f "$tmp"
exit $rc
