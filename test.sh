#!/usr/bin/env bash
# Builds, then runs the xunit tests (tests/vb and tests/cs) under Xvfb with Mono.
# Ends with a line "N passed, N failed".
set -u
cd "$(dirname "$0")"
bash build.sh || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
assemblies=$(cd bin && ls Tests.VB.dll Tests.CS.dll 2>/dev/null)
rm -f test-results-*.xml
# The remote-server stand-in, with a fresh database, for the tests (unless one already listens).
server_up() { (exec 3<>/dev/tcp/127.0.0.1/18080) 2>/dev/null; }
if server_up; then echo "Using the MUGRemoteServer already listening on 127.0.0.1:18080."; else
  (cd bin && exec mono MUGRemoteServer.exe > MUGRemoteServer.log 2>&1) &
  server_pid=$!
  trap 'kill $server_pid 2>/dev/null; wait $server_pid 2>/dev/null' EXIT
  for _ in $(seq 50); do server_up && break; sleep 0.2; done
fi
# Each test assembly in its own runner: Mono crashes when one runner loads both.
rc=0
for assembly in $assemblies; do
  (cd bin && timeout 2400 xvfb-run -a mono "$runner" "$assembly" -parallel none -noshadow -xml "../test-results-$assembly.xml" "$@") || rc=1
  [ -s "test-results-$assembly.xml" ] || { echo "$assembly: no results"; rc=1; }
done
count() { cat test-results-*.xml 2>/dev/null | grep -o "<assembly [^>]*" | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{n += $1} END {print n + 0}'; }
passed=$(count passed)
failed=$(( $(count failed) + $(count errors) ))
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$rc" -eq 0 ] && [ "${failed:-0}" -eq 0 ]
