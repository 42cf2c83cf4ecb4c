#!/usr/bin/env bash
# Brings up what SK0422 needs on this machine; safe to run again and again.
# - PostgreSQL 15 on localhost (stands in for the Oracle database), role/database sk0422, db/schema.sql loaded
# - CUPS with the cups-pdf queue "PDF" as the default printer (stands in for the store printer; PDFs land in ~/PDF)
set -e
here=$(cd "$(dirname "$0")/.." && pwd)

if ! pg_lsclusters -h | grep -q "^15 *main .*online"; then
    pg_ctlcluster 15 main start
fi
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname = 'sk0422'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE sk0422 LOGIN PASSWORD 'sk0422'\""
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname = 'sk0422'\"" | grep -q 1 ||
    su postgres -c "createdb -O sk0422 sk0422"
PGPASSWORD=sk0422 psql -q -h localhost -U sk0422 -d sk0422 -v ON_ERROR_STOP=1 -f "$here/db/schema.sql"

if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    cupsd
    for i in $(seq 1 20); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
fi
if ! lpstat -v PDF >/dev/null 2>&1; then
    lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
fi
lpadmin -d PDF
