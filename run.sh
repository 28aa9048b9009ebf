#!/bin/bash
# Builds BrasaVio, starts the SQL Server stand-in (stubs/SqlServer) on port 1433 and the SMTP stand-in
# (stubs/SmtpServer) on port 587 and the licensing stand-in (stubs/Licensing) on port 8085, and then
# the program, whose licence calls reach that stand-in through http_proxy.
set -e
cd "$(dirname "$0")"
dotnet build src -v q -nologo >/dev/null
dotnet build stubs/SqlServer -v q -nologo >/dev/null
dotnet build stubs/SmtpServer -v q -nologo >/dev/null
dotnet build stubs/Licensing -v q -nologo >/dev/null
stubs/SmtpServer/setup.sh
export LANG=en_US.UTF-8 MONO_IOMAP=all
export BRASAVIO_SCAN_DIR=${BRASAVIO_SCAN_DIR:-$HOME/.brasavio/card}
mkdir -p "$BRASAVIO_SCAN_DIR"
DATA=${BRASAVIO_DATA:-$HOME/.brasavio/brasavio.db}
mkdir -p "$(dirname "$DATA")"
[ -f /opscfg.txt ] || printf 'dtkey=S\ndpkey=localhost\ndsvr=BrasaVio\ndaun=no\ndun=frontdesk\ndpwd=desk\n' > /opscfg.txt
mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe --data "$DATA" --login frontdesk --password desk --schema src/Database/BrasaVio.sql &
SERVER=$!
mono stubs/SmtpServer/bin/Debug/net48/SmtpStandIn.exe --cert "$HOME/.brasavio/smtp/smtp.pfx" --mail "$HOME/.brasavio/mail" &
SMTP=$!
mono stubs/Licensing/bin/Debug/net48/LicensingStandIn.exe --port 8085 &
LICENSING=$!
trap 'kill $SERVER $SMTP $LICENSING' EXIT
for i in $(seq 1 60); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.5; done
http_proxy=http://127.0.0.1:8085 mono src/bin/Debug/net48/BrasaVio.exe
