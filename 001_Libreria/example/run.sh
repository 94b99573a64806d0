#!/usr/bin/env bash
# Starts the library's example: builds it, loads the program's schema and the library's into the
# database `libreria`, writes the settings file beside the exe and runs it under Mono on $DISPLAY.
set -euo pipefail
cd "$(dirname "$0")/../.."
dotnet build 001_Libreria/example/Ejemplo.vbproj -nologo -v q -clp:NoSummary
sed 's/`melrevo`/`libreria`/g' 002_melreVo/sql/schema.sql | mysql -uroot
mysql -uroot libreria < 001_Libreria/sql/schema.sql
mysql -uroot libreria -e 'DROP TABLE IF EXISTS ejemplo, ejemplo_sin_id'  # created again by the example
BIN=001_Libreria/example/bin/Debug/net48
eval "$(bash stubs/cups.sh "$BIN/spool")"   # default printer SPOOL for clsPrinter: $BIN/spool/SPOOL.ps
sed 's/DATABASE=melrevo;/DATABASE=libreria;/' 002_melreVo/melreVoodbc.txt > "$BIN/Ejemploodbc.txt"
cd "$BIN"
MONO_IOMAP=all DISPLAY="${DISPLAY:-:99}" exec mono Ejemplo.exe
