#!/usr/bin/env bash
# Starts melreVo: builds it, starts MariaDB if needed and loads the schema (the first time, while
# the database melrevo does not exist), puts the settings file and the report folder beside the exe
# (the first time), starts the printer stand-in SPOOL (stubs/cups.sh, pages to spool/ beside the
# exe) and runs it under Mono on $DISPLAY (an Xvfb on :99 is started when no display is set).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build 002_melreVo/src/melreVo.vbproj -nologo -v q -clp:NoSummary
service mariadb status >/dev/null 2>&1 || service mariadb start
mysql -uroot melrevo -e '' 2>/dev/null || mysql -uroot < 002_melreVo/sql/schema.sql
BIN=002_melreVo/src/bin/Debug/net48
[ -f "$BIN/melreVoodbc.txt" ] || cp 002_melreVo/melreVoodbc.txt "$BIN/"
cp -rn 002_melreVo/reportes "$BIN/"
eval "$(bash stubs/cups.sh "$BIN/spool")"   # default printer SPOOL: $BIN/spool/SPOOL.ps
if [ -z "${DISPLAY:-}" ]; then
  export DISPLAY=:99
  pgrep -x Xvfb >/dev/null || { Xvfb :99 -screen 0 1280x900x24 >/dev/null 2>&1 & sleep 2; }
fi
cd "$BIN"
MONO_IOMAP=all exec mono melreVo.exe
