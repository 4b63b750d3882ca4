#!/bin/sh
# Builds the three parts and the tests, then runs the tests under Mono on a virtual X display,
# with a registry of their own (HOME).
set -e
cd "$(dirname "$0")/.."
dotnet build GalsaLia.slnx -c Release
export HOME="$(mktemp -d)" MONO_IOMAP=all
xvfb-run -a sh -c 'mono tests/SelviTix.Tests/bin/Release/net48/SelviTix.Tests.exe && mono tests/GalsaLia.Tests/bin/Release/net48/GalsaLia.Tests.exe'
