#!/bin/bash
# Builds the program, installs the sample files where Main looks for them (as the device's
# installer did) and starts it on $DISPLAY, or on a virtual display when there is none.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/src/TSSPDA.vbproj" -c Release -o "$here/out" -nologo -v q -clp:ErrorsOnly
install="/Program Files/The Survey System PDA"
mkdir -p "$install"
for f in "$here"/samples/*; do
    [ -e "/My Documents/TSS/$(basename "$f")" ] || cp "$f" "$install/"
done
export MONO_IOMAP=all PATH="$here/stubs:$PATH"
cd "$here/out"
if [ -n "$DISPLAY" ]; then exec mono TSSPDA.exe; else exec xvfb-run -a mono TSSPDA.exe; fi
