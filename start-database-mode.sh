#!/usr/bin/env bash
# Starts LegalDocumentSign in working mode L on this machine: PostgreSQL and the SQL Server stand-in
# with the schema and the sample data of stubs/SqlServer loaded afresh, the SOLRIFEN stand-in, a Classic storage
# folder with the sample documents, and a server.dat beside the program that points at them.
# Choose "Veza na ..." (L) in Postavke on the first start, then log in as signer / tajna.
set -euo pipefail
cd "$(dirname "$0")"
data=${LDS_DATA:-/tmp/lds}
program=003_LegalDocumentSign/src/bin/Debug/net48
dotnet build -nologo -v q 003_LegalDocumentSign/src/LegalDocumentSign.vbproj >/dev/null
dotnet build -nologo -v q stubs/SOLRIFEN/SOLRIFENServer.csproj >/dev/null
bash stubs/SqlServer/start.sh
standin="dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll"
$standin --run <(echo "DROP TABLE IF EXISTS users, config, signer_group, karton, Service_queue, PropertyList, Files")
$standin --run 003_LegalDocumentSign/sql/schema.sql
$standin --run stubs/SqlServer/sample.sql
for root in "$data/storage" "$data/solrifen"; do
    mkdir -p "$root/spisi" "$root/predmeti"
    [ -f "$root/spisi/ugovor.txt" ] || echo "Ugovor o djelu" > "$root/spisi/ugovor.txt"
    [ -f "$root/predmeti/tuzba.txt" ] || echo "Tužba" > "$root/predmeti/tuzba.txt"
done
if ! (exec 3<>/dev/tcp/127.0.0.1/8085) 2>/dev/null; then
    nohup mono stubs/SOLRIFEN/bin/Debug/net48/SOLRIFENServer.exe --port 8085 --root "$data/solrifen" --app ldsign --user signer:tajna </dev/null >"$data/solrifen.log" 2>&1 &
fi
# server.dat is the file format's DES encryption, with the key and IV the program holds.
hex() { sed -n "s/.*$1 As String = \"\(.*\)\"/\1/p" 003_LegalDocumentSign/src/Variables.vb | base64 -d | od -An -tx1 | tr -d ' \n'; }
printf '<connections><connection><guid>6f1c2b7e-0d1a-4c55-9d3e-5a8a4e0c9b11</guid><name>SQL Server stand-in</name><server>127.0.0.1,%s</server><username>lds</username><password>lds</password><catalog>odvjetnik</catalog><path>%s</path></connection></connections>' \
    "${LDS_SQL_PORT:-14330}" "$data/storage" |
    openssl enc -des-cbc -K "$(hex sCryptoKey)" -iv "$(hex sCryptoIV)" -provider legacy -provider default | base64 -w0 > "$program/server.dat"
MONO_IOMAP=all exec mono "$program/LegalDocumentSign.exe"
