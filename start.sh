#!/usr/bin/env bash
# Builds and starts 多項式の乗法指南 under Mono; with the argument 一括検証, the batch check screen.
set -e
cd "$(dirname "$0")"
source .ci/prepare
dotnet build src -c Release -v q -nologo
exec mono src/bin/Release/net48/part.exe "$@"
