# Starts the stand-ins of stubs/ on this machine and points the programs' settings at them.
# Source it from bash:  source stubs/start.sh [RUNDIR]   (RUNDIR defaults to .stubrun; it gets a
# fresh copy of the seed data and manifests, the stand-ins' logs and the mails they receive). stop_stubs ends them.
CFD_STUBS="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
CFD_STUB_RUN="$(mkdir -p "${1:-.stubrun}" && cd "${1:-.stubrun}" && pwd)"
export CFD_SQL_DATA="$CFD_STUB_RUN/sqlserver-data.json"
export CFD_UPDATE_MANIFEST_URL="http://127.0.0.1:18080/download/CfdDataLoader/DeploymentManifest.xml"
export CFD_UPDATE_FTP_URL="ftp://127.0.0.1:18021" CFD_UPDATE_FTP_USER="cfdupdate" CFD_UPDATE_FTP_PASSWORD="Upd4te-Stub"
export CFD_IG_LIVE_URL="http://127.0.0.1:18080/live" CFD_IG_DEMO_URL="http://127.0.0.1:18080/demo"
export CFD_IP_ECHO_URL="http://127.0.0.1:18080/ip"
export CFD_SMTP_HOST="localhost" CFD_SMTP_PORT="18025" CFD_MAIL_FOLDER="$CFD_STUB_RUN/mail"
# The mail stand-in's certificate, made once and trusted by this machine (and so by Mono).
CFD_SMTP_CERT=/usr/local/share/ca-certificates/cfd-smtp-stub.crt CFD_SMTP_KEY=/etc/ssl/private/cfd-smtp-stub.key
if [ ! -f "$CFD_SMTP_CERT" ] || [ ! -f "$CFD_SMTP_KEY" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" \
    -keyout "$CFD_SMTP_KEY" -out "$CFD_SMTP_CERT" 2>/dev/null
  update-ca-certificates > /dev/null 2>&1
fi
cp "$CFD_STUBS/sqlserver-seed.json" "$CFD_SQL_DATA"
# The manifests served are a copy in RUNDIR/update: copying next/DeploymentManifest.xml over it announces a newer version.
rm -rf "$CFD_STUB_RUN/update" && cp -r "$CFD_STUBS/update" "$CFD_STUB_RUN/update"
/usr/bin/python3 "$CFD_STUBS/sqlserver.py" "$CFD_SQL_DATA" 14330 > "$CFD_STUB_RUN/sqlserver.log" 2>&1 &
CFD_STUB_PIDS="$!"
/usr/bin/python3 "$CFD_STUBS/httpserver.py" "$CFD_STUBS/broker-seed.json" "$CFD_STUB_RUN/update" 18080 > "$CFD_STUB_RUN/httpserver.log" 2>&1 &
CFD_STUB_PIDS="$CFD_STUB_PIDS $!"
/usr/bin/python3 "$CFD_STUBS/ftpserver.py" "$CFD_STUBS/../bin" "$CFD_UPDATE_FTP_USER" "$CFD_UPDATE_FTP_PASSWORD" 18021 > "$CFD_STUB_RUN/ftpserver.log" 2>&1 &
CFD_STUB_PIDS="$CFD_STUB_PIDS $!"
/usr/bin/python3 "$CFD_STUBS/smtpserver.py" "$CFD_MAIL_FOLDER" "$CFD_SMTP_CERT" "$CFD_SMTP_KEY" 18025 > "$CFD_STUB_RUN/smtpserver.log" 2>&1 &
CFD_STUB_PIDS="$CFD_STUB_PIDS $!"
stop_stubs() { kill $CFD_STUB_PIDS 2>/dev/null || true; }
for port in 14330 18080 18021 18025; do
  for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
done
