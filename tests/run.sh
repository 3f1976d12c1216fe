#!/usr/bin/env bash
# Builds and runs all tests under Xvfb, with HOME and Mono's registry in fresh temporary folders, the
# Mono config that lets SerialPort open a pty, paths with "\" mapped, and the single-byte Finnish
# locale (Encoding.Default Windows-1252, as on Windows). As root: the tests link /dev/ttyUSB3 and
# print on a CUPS-PDF printer.
set -e
cd "$(dirname "$0")"
tmp=$(mktemp -d)
mkdir -p "$tmp/home/.mono" "$tmp/registry"
cp ../stubs/mono-config "$tmp/home/.mono/config"
# A CUPS-PDF printer as the default printer; its pages land in /root/PDF.
pgrep -x cupsd >/dev/null || /usr/sbin/cupsd
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_noopt.ppd -E
lpadmin -d PDF
export HOME=$tmp/home MONO_REGISTRY_PATH=$tmp/registry MONO_IOMAP=all LANG=fi_FI
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test TalvoLin.Tests.vbproj --blame-hang-timeout 5m "$@"
