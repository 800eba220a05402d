#!/usr/bin/env bash
# Installs what is missing, builds both parts and runs all their tests under Xvfb.
set -u
cd "$(dirname "$0")"
need=""
for p in mono-devel xvfb xauth python3-pyftpdlib libmono-webbrowser4.0-cil; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $need || exit 1
fi
export MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit XDG_DATA_HOME=$(mktemp -d)
rc=0
lib=001_ClassLibrary1/tests/bin/Debug/net48
app=002_20110225SelteLioWebseiteauslesen/tests/bin/Debug/net48
dotnet build 001_ClassLibrary1/tests -v q -nologo && dotnet build 002_20110225SelteLioWebseiteauslesen/tests -v q -nologo || exit 1
timeout 900 xvfb-run -a mono "$app/xunit.console.exe" "$lib/ClassLibrary1.Tests.dll" -noappdomain -parallel none || rc=1
timeout 900 xvfb-run -a mono "$app/xunit.console.exe" "$app/20110225SelteLioWebseiteauslesen.Tests.dll" -noappdomain -parallel none || rc=1
exit $rc
