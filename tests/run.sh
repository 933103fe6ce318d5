#!/usr/bin/env bash
# Builds everything and runs the tests under Mono, with the stand-ins of stubs/ (speech to WAV
# files, the desktop opener, the web servers) and a display from Xvfb when there is none.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build yRead3.slnx -nologo -v q
work=$(mktemp -d)
export XDG_DATA_HOME="$work/data" XDG_OPEN_LOG="$work/xdg-open.log" SPEECH_OUT_DIR="$work/speech"
export PATH="$PWD/stubs/bin:$PATH" MONO_IOMAP=all
bin=tests/yRead3.Tests/bin/Debug/net48
run=(mono "$bin/xunit.console.exe" "$bin/yRead3.Tests.dll" -noappdomain -parallel none "$@")
if [ -n "${DISPLAY:-}" ]; then "${run[@]}"; else xvfb-run -a -s "-screen 0 1024x768x24" "${run[@]}"; fi
