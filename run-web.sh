#!/usr/bin/env bash
# Starts a web site as a new user would: builds, starts the local MariaDB, creates and updates the
# database when needed, starts the SMTP stand-in (stubs/SmtpService/run.sh), then serves the site's
# folder on 127.0.0.1 with stubs/WebHost, the stand-in for xsp4 (Debian's xsp4 does not start on
# Mono 6.8). Open the printed address and log on.
# usage: ./run-web.sh support|subcontractor [port]   (support = 001 on 8081, subcontractor = 004 on 8082)
set -euo pipefail
cd "$(dirname "$0")"
case "${1:-support}" in
  support|001) site=001_part/src; dll=AlroNix.Support.Web.dll; port=${2:-8081} ;;
  subcontractor|004) site=004_part/src; dll=AlroNix.Contractor.Web.dll; port=${2:-8082} ;;
  *) echo "usage: $0 support|subcontractor [port]" >&2; exit 2 ;;
esac
dotnet build AlroNix.sln -v q -nologo
./db.sh alronix
mono stubs/DBUpdater/bin/Debug/DBUpdater.exe "$site/bin/$dll" "XpoProvider=MySql;Server=127.0.0.1;User ID=root;Password=;Database=alronix"
stubs/SmtpService/run.sh alronix
echo "http://127.0.0.1:$port/Default.aspx"
exec mono stubs/WebHost/bin/Debug/WebHost.exe --port "$port" --address 127.0.0.1 --root "$site"
