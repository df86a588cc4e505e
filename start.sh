#!/usr/bin/env bash
# Starts pxTemps with its stand-ins: a fresh copy of the sample registry (stubs/registry) and the
# stand-in server (stubs/servidor) at the address that the sample's servidor value names.
# TARIFICACIO=0 starts a free session instead of the sample's paid one.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q >/dev/null
dotnet build stubs/servidor -nologo -v q >/dev/null
reg=$(mktemp -d)
cp -r stubs/registry/. "$reg"
sed -i "s|\"tarificacio\" type=\"string\">1<|\"tarificacio\" type=\"string\">${TARIFICACIO:-1}<|" "$reg/LocalMachine/software/puntxarxa/usuari/values.xml"
mono stubs/servidor/bin/Debug/net48/servidor.exe http://127.0.0.1:8642/ stubs/servidor/usuaris.txt &
servidor=$!
trap 'kill $servidor; rm -rf "$reg"' EXIT
MONO_REGISTRY_PATH="$reg" MONO_IOMAP=all mono src/bin/Debug/net48/pxTemps.exe
