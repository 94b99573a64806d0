#!/usr/bin/env bash
# Stands in for the Windows printer that System.Drawing.Printing (001_Libreria/src/clsPrinter.vb,
# mb.impresoraDefault, llenarPrinter, SetPrinter) prints to: under Mono that printing goes through
# CUPS. Starts a private CUPS server (cupsd, packages cups-daemon cups-client cups-core-drivers,
# without recommends) listening only on a socket in <spool>/.cups, with one printer SPOOL (the
# default one) whose pages are written as PostScript to <spool>/SPOOL.ps, each job replacing the
# last. Usage: eval "$(bash stubs/cups.sh [spool])" (spool defaults to $STUBS_SPOOL); it prints
# the CUPS_SERVER setting that points a process at that server. Started once per spool folder.
set -euo pipefail
SPOOL="$(mkdir -p "${1:-$STUBS_SPOOL}" && cd "${1:-$STUBS_SPOOL}" && pwd)"
D="$SPOOL/.cups"
if ! lpstat -h "$D/cups.sock" -r 2>/dev/null | grep -q "is running"; then
  mkdir -p "$D/spool/tmp" "$D/cache" "$D/state" "$D/ppd"
  cat > "$D/cups-files.conf" <<EOF
FileDevice Yes
ServerRoot $D
RequestRoot $D/spool
TempDir $D/spool/tmp
CacheDir $D/cache
StateDir $D/state
ErrorLog $D/error_log
AccessLog $D/access_log
PageLog $D/page_log
SystemGroup root
EOF
  cat > "$D/cupsd.conf" <<EOF
Listen $D/cups.sock
Browsing No
WebInterface No
DefaultAuthType None
<Policy default>
  <Limit All>
    Order deny,allow
  </Limit>
</Policy>
EOF
  cat > "$D/spool.ppd" <<'EOF'
*PPD-Adobe: "4.3"
*FormatVersion: "4.3"
*FileVersion: "1.0"
*LanguageVersion: English
*LanguageEncoding: ISOLatin1
*PCFileName: "SPOOL.PPD"
*Manufacturer: "Stub"
*Product: "(Spool)"
*ModelName: "Spool"
*ShortNickName: "Spool"
*NickName: "Spool"
*PSVersion: "(3010.000) 0"
*LanguageLevel: "3"
*ColorDevice: False
*DefaultColorSpace: Gray
*OpenUI *PageSize: PickOne
*DefaultPageSize: Letter
*PageSize Letter: "<</PageSize[612 792]>>setpagedevice"
*CloseUI: *PageSize
*OpenUI *PageRegion: PickOne
*DefaultPageRegion: Letter
*PageRegion Letter: "<</PageSize[612 792]>>setpagedevice"
*CloseUI: *PageRegion
*DefaultImageableArea: Letter
*ImageableArea Letter: "18 36 594 756"
*DefaultPaperDimension: Letter
*PaperDimension Letter: "612 792"
EOF
  chmod 644 "$D"/*.conf "$D/spool.ppd"
  cupsd -c "$D/cupsd.conf" -s "$D/cups-files.conf"
  for i in $(seq 50); do [ -S "$D/cups.sock" ] && break; sleep 0.1; done
  lpadmin -h "$D/cups.sock" -p SPOOL -E -v "file://$SPOOL/SPOOL.ps" -P "$D/spool.ppd" 2>/dev/null   # warns that PPD drivers are deprecated
  lpadmin -h "$D/cups.sock" -d SPOOL
fi
echo "export CUPS_SERVER=$D/cups.sock"
