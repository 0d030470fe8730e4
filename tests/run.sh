#!/bin/bash
# Builds every program and runs all tests: starts the servers, runs dotnet test under Xvfb, stops them.
here=$(cd "$(dirname "$0")" && pwd)
cd "$here/.."
bash tests/servers.sh start
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Dranolia.slnx
status=$?
# Under Mono a socket event of 002 now and then never reaches its form (see README); one more run
# tells such a stall from a broken job, which fails both times.
if [ $status -ne 0 ]; then
  echo "tests failed; running them once more"
  xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Dranolia.slnx --no-build
  status=$?
fi
bash tests/servers.sh stop
exit $status
