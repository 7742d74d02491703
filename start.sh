#!/usr/bin/env bash
# Starts the program (006_CVSoil) on Mono; without a display it runs under xvfb-run.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build 006_CVSoil/src/CVSoil.vbproj -c Release -nologo -v q
exe="006_CVSoil/src/bin/${BUILD_SLOT:+$BUILD_SLOT/}Release/net48/CVSoil.exe"
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe" "$@"; else exec xvfb-run -a mono "$exe" "$@"; fi
