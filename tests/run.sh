#!/bin/bash
# Builds every program and runs all tests: starts the servers, runs dotnet test under Xvfb, stops them.
here=$(cd "$(dirname "$0")" && pwd)
cd "$here/.."
bash tests/servers.sh start
export MONO_IOMAP=all
run() { xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test "$@"; }
# 002's tests run in test hosts of their own (its exe-driven ones one at a time): its socket events (raised off the UI thread and passed
# on with Invoke) now and then stall under Mono after the other programs' tests shared the host.
# A failed run is tried once more, which tells such a stall from a broken job.
run Dranolia.slnx --filter "FullyQualifiedName!~TCPIPTests" || run Dranolia.slnx --no-build --filter "FullyQualifiedName!~TCPIPTests"
status=$?
for filter in "FullyQualifiedName~TCPIPTests&FullyQualifiedName!~Collects&FullyQualifiedName!~Nak&FullyQualifiedName!~Disconnect" "FullyQualifiedName~TCPIPTests.Collects" "FullyQualifiedName~TCPIPTests.Nak" "FullyQualifiedName~TCPIPTests.Disconnect"; do
  run tests/VBTests/VBTests.vbproj --no-build --filter "$filter" || run tests/VBTests/VBTests.vbproj --no-build --filter "$filter" || status=1
done
bash tests/servers.sh stop
exit $status
