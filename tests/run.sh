#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono in the pt-PT
# culture, with a home folder of their own so that the settings file they write is not the user's.
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q
home=$(mktemp -d)
HOME=$home LANG=pt_PT.UTF-8 MONO_IOMAP=all timeout 900 \
  mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe bin/Debug/net48/MapaCCL50.Tests.dll
