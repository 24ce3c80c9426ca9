#!/bin/bash
# Start command (stand-in for the ERP's part): in the build's output folder it makes
# empresa.mdb, emp01.mdb and bancos.mdb from the schema where they are missing (SQLite files,
# read by the OleDb stand-in in OleDb.vb), writes the company code into the VB settings store
# (Mono's registry) where it is unset, and starts the program under Mono.
# Use: bash stubs/iniciar.sh [pasta de saída]   (CODIGO_EMPRESA=n escolhe a empresa, padrão 1)
set -e
PASTA="${1:-$(dirname "$0")/../src/bin/Debug/net48}"
cd "$PASTA"
for banco in empresa emp01 bancos; do
    [ -f "$banco.mdb" ] || sqlite3 "$banco.mdb" < "BancoDeDados/$banco.sql"
done
REG="$HOME/.mono/registry/CurrentUser/software/vb and vba program settings/garmevio/empresa"
if ! grep -qs 'name="CódigoDaEmpresa"' "$REG/values.xml"; then
    mkdir -p "$REG"
    [ -f "$REG/values.xml" ] || echo '<values>' > "$REG/values.xml"
    sed -i '/<\/values>/d' "$REG/values.xml"
    printf '<value name="CódigoDaEmpresa" type="string">%s</value>\n</values>\n' "${CODIGO_EMPRESA:-1}" >> "$REG/values.xml"
fi
LANG=pt_BR.UTF-8 MONO_IOMAP=all exec mono LeituraDeRetornoRemessa.exe
