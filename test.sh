#!/usr/bin/env bash
# Builds pxTemps, its stand-ins and its tests, then runs the tests under Mono on a fresh registry
# folder, with the stand-in sc.exe on PATH. Windows need a display (DISPLAY, e.g. Xvfb).
set -e
cd "$(dirname "$0")"
dotnet build tests -nologo -v q
bin="$PWD/tests/bin/Debug/net48"
reg=$(mktemp -d)
trap 'rm -rf "$reg"' EXIT
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
chmod +x "$bin/sc.exe"
PATH="$bin:$PATH" MONO_REGISTRY_PATH="$reg" MONO_IOMAP=all mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" "$bin/pxTemps.Tests.dll"
