#!/usr/bin/env bash
# Builds src, stubs/, the host example and the tests, then runs the tests under Mono (Xvfb for forms).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build example/Example.vbproj -v q -nologo
dotnet build tests/ActiveXtender.Tests.vbproj -v q -nologo
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/bin/Debug/net48
# The project keeps state in modules (the host, the property registry), so tests run one at a time.
out=$(mktemp)
set +e
MONO_IOMAP=all xvfb-run -a mono "$runner" ActiveXtender.Tests.dll -noappdomain -parallel none | tee "$out"
rc=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$out" |
  while read -r t e f s; do echo "$((t - f - s)) passed, $((f + e)) failed"; done
exit "$rc"
