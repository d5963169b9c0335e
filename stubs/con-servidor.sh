#!/usr/bin/env bash
# Runs a command beside the SQL Server stand-in: maps servidor.example to this machine, signs in
# through stubs/ntlm-usuario, starts the stand-in on the data folder given first, runs the rest
# of the line and stops the stand-in when it ends.
stubs=$(cd "$(dirname "$0")" && pwd)
grep -qw servidor.example /etc/hosts || echo "127.0.0.1 servidor.example" >> /etc/hosts
export NTLM_USER_FILE=$stubs/ntlm-usuario
mono "$stubs/bin/Debug/net48/ServidorSql.exe" "$1" &
servidor=$!
trap 'kill $servidor' EXIT
shift
for intento in $(seq 50); do
  (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break
  sleep 0.2
done
"$@"
