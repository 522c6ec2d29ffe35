#!/usr/bin/env bash
# Builds src, stubs/, the host example and the tests, then runs the tests under Mono (Xvfb for forms).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build example/Example.vbproj -v q -nologo
dotnet build tests/ActiveXtender.Tests.vbproj -v q -nologo
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a mono "$runner" ActiveXtender.Tests.dll -noappdomain -parallel none
