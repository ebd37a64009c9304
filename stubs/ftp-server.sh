#!/usr/bin/env bash
# Stand-in for the download server: Debian's pyftpdlib, a real FTP server, on 127.0.0.1. It serves
# FOLDER/MassPosDownload, filled with small sample files under every package name that
# Frm_DownloadMassPos fetches or starts, for 32 and for 64 bit, and one file that none of its
# name filters take.
# Usage: stubs/ftp-server.sh FOLDER [PORT [USER [PASSWORD]]]   (defaults: 2121 user password)
set -euo pipefail
folder=$1 port=${2:-2121} user=${3:-user} password=${4:-password}
mkdir -p "$folder/MassPosDownload"
for name in winrar_32.exe winrar_64.exe CRRuntime_32bit_13_0_15.msi CRRuntime_64bit_13_0_15.msi \
    "MASS POS Setup.msi" SqlServerExpress_32 SqlServerExpress_64 AnyDesk.exe notes.txt; do
    echo "sample $name from the FTP stand-in" > "$folder/MassPosDownload/$name"
done
exec /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$port" -d "$folder" -u "$user" -P "$password"
