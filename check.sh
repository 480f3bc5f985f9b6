#!/bin/bash
# Installs what is missing (as root, from Debian's packages), builds every project and runs all
# tests under Xvfb, with the printer stand-in started.
set -e
cd "$(dirname "$0")"
packages="mono-runtime mono-devel libmono-system-windows-forms4.0-cil libmono-system-xml-linq4.0-cil
  xvfb xauth xdotool poppler-utils cups printer-driver-cups-pdf"
missing=$(for p in $packages; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -q >/dev/null
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $missing >/dev/null
fi
bash stubs/printer.sh >/dev/null
dotnet build Elneto.slnx -nologo -v q
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe)
# -noreset: the X server must not reset (and refuse the next program) whenever its last client leaves.
MONO_IOMAP=all xvfb-run -a -s "-noreset -screen 0 1024x768x24" mono "$runner" bin/tests/Tests.dll
