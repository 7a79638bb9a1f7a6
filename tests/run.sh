#!/usr/bin/env bash
# Builds both programs and their tests, then runs the tests under Mono. Needs an X display
# (xvfb-run gives one) and, for the upload test, the upload server's stand-in running.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all ALSA_CONFIG_PATH="$PWD/stubs/asound.conf"
dotnet build tests/Collector.Tests -nologo -v q || exit 1
dotnet build tests/Workout.Tests -nologo -v q || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
results=$(mktemp -d)
status=0 passed=0 failed=0
for name in Collector Workout; do
  # The workout program finds its cues and temp file below the folder it runs in.
  (cd "tests/$name.Tests/bin/Debug/net48" && mono "$runner" "$name.Tests.dll" -parallel none -xml "$results/$name.xml" 2> >(grep -v '^ALSA lib' >&2)) || status=1
  total=$(grep -o '<assembly [^>]*' "$results/$name.xml" | grep -o ' total="[0-9]*"' | tr -dc 0-9)
  ok=$(grep -o '<assembly [^>]*' "$results/$name.xml" | grep -o ' passed="[0-9]*"' | tr -dc 0-9)
  passed=$((passed + ${ok:-0})) failed=$((failed + ${total:-0} - ${ok:-0}))
done
echo "tests: $passed passed, $failed failed"
[ "$passed" -gt 0 ] || status=1
exit $status
