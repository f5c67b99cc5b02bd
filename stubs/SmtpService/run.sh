#!/usr/bin/env bash
# Started by run-win.sh and run-web.sh: starts the SMTP stand-in on 127.0.0.1 unless one answers
# there, and points the program's mail settings (WebParameters in database $1) at it while they
# name no server. Settings: ALRONIX_SMTP_HOST (127.0.0.1), ALRONIX_SMTP_PORT (2525),
# ALRONIX_SMTP_USER and ALRONIX_SMTP_PASSWORD (alronix; the stand-in takes any; the e-mail send
# queue refuses to send without a password), ALRONIX_SMTP_DIR (where the messages are
# stored, /tmp/alronix-smtp).
set -euo pipefail
cd "$(dirname "$0")"
host=${ALRONIX_SMTP_HOST:-127.0.0.1}
port=${ALRONIX_SMTP_PORT:-2525}
if ! (exec 3<>/dev/tcp/$host/$port) 2>/dev/null; then
  (mono bin/Debug/SmtpService.exe "${ALRONIX_SMTP_DIR:-/tmp/alronix-smtp}" "$port" > /tmp/alronix-smtp.log 2>&1 &)
  sleep 1
fi
mysql --protocol=tcp -h127.0.0.1 -P3306 -uroot "${1:-alronix}" \
  -e "UPDATE WebParameters SET SMTPHost='$host', SMTPPort=$port, SMTPUserName='${ALRONIX_SMTP_USER:-alronix}', EnableSsl=0 WHERE COALESCE(SMTPHost,'')='';
      UPDATE WebParameters SET SMTPPassword='${ALRONIX_SMTP_PASSWORD:-alronix}' WHERE SMTPHost='$host' AND COALESCE(SMTPPassword,'')=''"
