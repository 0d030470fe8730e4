#!/bin/bash
# Builds every program and runs all tests: starts the servers, runs dotnet test under Xvfb, stops them.
here=$(cd "$(dirname "$0")" && pwd)
cd "$here/.."
bash tests/servers.sh start
export MONO_IOMAP=all
# -m:1: the two test projects one after the other, as both work in the test host's own folder and empty it.
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Dranolia.slnx -m:1
status=$?
bash tests/servers.sh stop
exit $status
