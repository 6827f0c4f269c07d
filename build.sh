#!/usr/bin/env bash
# Builds every part into bin/ and runs the tests under Mono (windows under Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -o bin/libimagehlp.so stubs/imagehlp/imagehlp.c
dotnet build IxtaZa.slnx -nologo -v:q
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
export MONO_IOMAP=all
set +e
xvfb-run -a mono "$runner" bin/IxtaZa.Tests.dll --noresult --labels=Off "$@" | tee bin/test-output.txt
rc=${PIPESTATUS[0]}
sed -nE 's/^ *Test Count: [0-9]+, Passed: ([0-9]+), Failed: ([0-9]+).*/\1 passed, \2 failed/p' bin/test-output.txt
exit "$rc"
