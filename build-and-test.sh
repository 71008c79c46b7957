#!/bin/bash
# Builds every part of the suite into bin/ and runs all the tests (under Xvfb when there is no display).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
export PATH="$PWD/stubs/vbnc:$PATH"
dotnet build MelleNorSuite.slnx -nologo -v:q -clp:ErrorsOnly
if [ -z "$DISPLAY" ]; then
  xvfb-run -a -s "-screen 0 1280x1024x24" mono bin/Tests.exe "$@"
else
  mono bin/Tests.exe "$@"
fi
