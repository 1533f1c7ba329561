#!/bin/bash
# Builds and runs the tests: the database stand-in started, then the xUnit runner (mono) under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
bash stubs/pg-start.sh
dotnet build tests/H1246JS.Tests.vbproj -nologo -v q
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono tests/bin/Debug/net48/H1246JS.Tests.exe
