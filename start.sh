#!/usr/bin/env bash
# Starts the program with its stand-ins on this machine: the portal (stubs/portal.py), the logger
# (stubs/logger.py) and an FTP server (pyftpdlib), all on loopback; data lands in ./run/.
set -u
cd "$(dirname "$0")"
run=$PWD/run; mkdir -p "$run/daten" "$run/ftp"
exe=$PWD/002_20110225SelteLioWebseiteauslesen/src/bin/Debug/net48/20110225SelteLioWebseiteauslesen.exe
dotnet build 002_20110225SelteLioWebseiteauslesen/src -v q -nologo >/dev/null || exit 1
/usr/bin/python3 stubs/portal.py --host 127.0.0.1 --port 8088 2>"$run/portal.log" & p1=$!
/usr/bin/python3 stubs/logger.py --host 127.0.0.2 --port 80 2>"$run/logger.log" & p2=$!
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 2121 -w -d "$run/ftp" -u "<ftp-user>" -P "<ftp-password>" 2>"$run/ftp.log" & p3=$!
trap 'kill $p1 $p2 $p3 2>/dev/null' EXIT INT TERM
# The settings live where Mono keeps them for this exe; the first start writes them, later starts keep what was saved.
export XDG_DATA_HOME=$run/settings
cfg=$XDG_DATA_HOME/20110225SelteLioWebseiteauslesen/20110225SelteLioWebseiteauslesen.exe_Url_$(printf 'file://%s' "$exe" | sha1sum | cut -c1-40)/user.config
if [ ! -f "$cfg" ]; then
  mkdir -p "$(dirname "$cfg")"
  s() { printf '<setting name="%s" serializeAs="String"><value>%s</value></setting>\n' "$1" "$2"; }
  cat >"$cfg" <<XML
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <configSections>
    <sectionGroup name="userSettings" type="System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">
      <section name="_2011_02_25_SelteLio_Webseite_auslesen.My.MySettings" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" requirePermission="false" />
    </sectionGroup>
  </configSections>
  <userSettings><_2011_02_25_SelteLio_Webseite_auslesen.My.MySettings>
$(s Speicherort "$run/daten/"; s Standort Home; s LoggerHome 127.0.0.2; s LoggerPellarex 127.0.0.2; s PhotonServer http://127.0.0.1:8088; s FtpServer 127.0.0.1:2121; s Aktualisierung False)
</_2011_02_25_SelteLio_Webseite_auslesen.My.MySettings></userSettings>
</configuration>
XML
fi
export MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit
if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a -s "-screen 0 1280x800x24" mono "$exe"; fi
