#!/usr/bin/env bash
# Builds the program and starts it in its own folder, beside its settings and language file.
# Under no display, run it as: xvfb-run -a ./run.sh
set -e
cd "$(dirname "$0")"
dotnet build SFC3KCSharpSample/src/SFC3KCSharpSample.csproj -nologo -v q
cd SFC3KCSharpSample/src/bin/Debug/net48
MONO_IOMAP=all exec mono SFC3KCSharpSample.exe
