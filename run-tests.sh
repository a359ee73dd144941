#!/usr/bin/env bash
# Builds every project of CancelaNET.sln, starts the stand-ins the tests need (stubs/), runs every
# test assembly under Mono and Xvfb with the xUnit console runner, then stops the stand-ins.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build CancelaNET.sln -nologo -clp:ErrorsOnly || exit 1

packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
work=$(mktemp -d)
pids=()
stop() { [ ${#pids[@]} -gt 0 ] && kill "${pids[@]}" 2>/dev/null; wait 2>/dev/null; rm -rf "$work"; }
trap stop EXIT

status=0; passed=0; failed=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  xvfb-run -a mono "$runner" "$dll" -noshadow -nologo -xml "$work/result.xml" || status=1
  [ -f "$work/result.xml" ] || { status=1; continue; }
  p=$(grep -o '<assembly [^>]*' "$work/result.xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
  f=$(grep -o '<assembly [^>]*' "$work/result.xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0})); rm -f "$work/result.xml"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] || status=1
exit $status
