#!/bin/sh
# Stand-in for Jw_cad (not Jw_cad): does Jw_cad's part of an external transformation.
# Copies a sample into a fresh folder as JWC_TEMP.TXT, runs the program there and,
# when it ends, prints the JWC_TEMP.TXT that Jw_cad would read back.
# Usage: stubs/jwcad/run.sh [sample]   (default rectangles.txt; a name here or a path)
set -e
here=$(cd "$(dirname "$0")" && pwd)
sample=${1:-rectangles.txt}
[ -f "$sample" ] || sample=$here/$sample
exe=$here/../../src/bin/Debug/net48/WindowsAppJwwBldgEnsho.exe
dir=$(mktemp -d)
cp "$sample" "$dir/JWC_TEMP.TXT"
cd "$dir"
export MONO_IOMAP=all
rc=0
if [ -n "$DISPLAY" ]; then mono "$exe" || rc=$?; else xvfb-run -a mono "$exe" || rc=$?; fi
cat "$dir/JWC_TEMP.TXT"
exit $rc
