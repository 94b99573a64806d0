#!/usr/bin/env bash
# Builds every project and runs the tests under Mono against the local MariaDB (database
# melrevo_test, made from the program's schema and the library's). Needs MariaDB running and an X display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -nologo -v q -clp:NoSummary
mysql -uroot -e 'DROP DATABASE IF EXISTS melrevo_test'
sed 's/`melrevo`/`melrevo_test`/g' 002_melreVo/sql/schema.sql | mysql -uroot
mysql -uroot melrevo_test < 001_Libreria/sql/schema.sql
export MONO_IOMAP=all DISPLAY="${DISPLAY:-:99}" STUBS_SPOOL="$PWD/tests/bin/spool"
eval "$(bash stubs/cups.sh)"   # a default printer SPOOL for System.Drawing.Printing (CUPS_SERVER)
set +e
timeout 1500 mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/Tests.dll -noshadow -noappdomain -parallel none | tee tests/bin/result.txt
rc=${PIPESTATUS[0]}
set -e
awk '/Total:/ {gsub(",",""); for (i=1;i<=NF;i++) {if ($i=="Total:") t=$(i+1); if ($i=="Failed:") f=$(i+1); if ($i=="Errors:") e=$(i+1)}} END {if (t == "") {print "0 passed, 1 failed"; exit 1} print t-f-e " passed, " f+e " failed"}' tests/bin/result.txt
exit $rc
