#!/bin/sh
# Builds the patcher and the ndstool stand-in, puts the tools and the patch archive into
# "$TEMP/twewy-esp" and starts the patcher with Mono on the current DISPLAY.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q
dotnet build stubs/ndstool -nologo -v q
export TEMP="${TEMP:-/tmp/parcheador}" MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
stubs/stage "$TEMP/twewy-esp"
exec mono src/bin/Debug/net48/ParcheadorTWEWYFinal.exe
