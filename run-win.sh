#!/usr/bin/env bash
# Starts the Windows program as a new user would: builds, starts the local MariaDB, the sign-in
# stand-in and the exchange-rate stand-in (stubs/MNBService), creates and updates the database when
# needed, starts the SMTP stand-in (stubs/SmtpService/run.sh), then runs AlroNix.Win.exe in its own
# folder under Mono (under Xvfb when there is no display). Log on with company ALRONIX
# (stubs/SignInService/companies.json).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# the SQL Server address XLSImportsVC names is this machine's MariaDB (stubs/SqlClient)
export ALRONIX_SQLCLIENT_SERVERS=${ALRONIX_SQLCLIENT_SERVERS:-192.168.1.143,1777=127.0.0.1}
# the password XLSImportsVC's KSZ import logs on to that server with (as sa)
export ALRONIX_KSZ_SQLPASSWORD=${ALRONIX_KSZ_SQLPASSWORD:-'<password>'}
dotnet build AlroNix.sln -v q -nologo
./db.sh alronix
if ! (exec 3<>/dev/tcp/127.0.0.1/8090) 2>/dev/null; then
  (mono stubs/SignInService/bin/Debug/SignInService.exe > /tmp/alronix-signin.log 2>&1 &)
  sleep 1
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/8091) 2>/dev/null; then
  (mono stubs/MNBService/bin/Debug/MNBService.exe > /tmp/alronix-mnb.log 2>&1 &)
  sleep 1
fi
exe=003_AlroNixWin/src/bin/Debug/AlroNix.Win.exe
mono stubs/DBUpdater/bin/Debug/DBUpdater.exe "$exe" "XpoProvider=MySql;Server=127.0.0.1;User ID=root;Password=;Database=alronix"
stubs/SmtpService/run.sh alronix
cd "$(dirname "$exe")"   # the program starts in its own folder, as an installed one does
if [ -n "${DISPLAY:-}" ]; then exec mono AlroNix.Win.exe "$@"; else exec xvfb-run -a -s "-screen 0 1280x1024x24" mono AlroNix.Win.exe "$@"; fi
