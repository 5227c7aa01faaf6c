#!/usr/bin/env bash
# Installs what a fresh machine lacks, builds all four parts, starts the stand-ins of stubs/ and
# runs the tests under a scratch user profile (HOME) and a virtual X display.
set -euo pipefail
cd "$(dirname "$0")"
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v openssl >/dev/null || need+=(openssl)
/usr/bin/python3 -c 'import pyftpdlib' 2>/dev/null || need+=(python3-pyftpdlib)
/usr/bin/python3 -c 'import aiosmtpd' 2>/dev/null || need+=(python3-aiosmtpd)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
dotnet build CfdDataLoader.slnx -nologo -v q
rm -rf .testrun && mkdir -p .testrun/home
source stubs/start.sh .testrun
trap stop_stubs EXIT
export HOME="$PWD/.testrun/home" MONO_IOMAP=all
xvfb-run -a dotnet test --no-build tests/CfdDataLoader.Tests.vbproj
