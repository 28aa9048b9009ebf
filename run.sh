#!/bin/bash
# Builds BrasaVio, starts the SQL Server stand-in (stubs/SqlServer) on port 1433 and the SMTP stand-in
# (stubs/SmtpServer) on port 587, and then the program.
set -e
cd "$(dirname "$0")"
dotnet build src -v q -nologo >/dev/null
dotnet build stubs/SqlServer -v q -nologo >/dev/null
dotnet build stubs/SmtpServer -v q -nologo >/dev/null
stubs/SmtpServer/setup.sh
export LANG=en_US.UTF-8 MONO_IOMAP=all
DATA=${BRASAVIO_DATA:-$HOME/.brasavio/brasavio.db}
mkdir -p "$(dirname "$DATA")"
[ -f /opscfg.txt ] || printf 'dtkey=S\ndpkey=localhost\ndsvr=BrasaVio\ndaun=no\ndun=frontdesk\ndpwd=desk\n' > /opscfg.txt
mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe --data "$DATA" --login frontdesk --password desk --schema src/Database/BrasaVio.sql &
SERVER=$!
mono stubs/SmtpServer/bin/Debug/net48/SmtpStandIn.exe --cert "$HOME/.brasavio/smtp/smtp.pfx" --mail "$HOME/.brasavio/mail" &
SMTP=$!
trap 'kill $SERVER $SMTP' EXIT
sleep 2
mono src/bin/Debug/net48/BrasaVio.exe
