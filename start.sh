#!/bin/bash
# Starts JK_Import_RO3 against the stand-ins: the database (stubs/db/start.sh), the settings that
# the program reads (the current user's registry, kept by Mono in ~/.mono/registry), then the
# program under Mono. The passwords are stored through JK_Kr: "lkgrnz" is optima, "zwnrm" admin.
set -e
cd "$(dirname "$0")"
bash stubs/db/start.sh
dotnet build src -o out -v q --nologo
R=~/.mono/registry/CurrentUser/software/jk/jkimportro3
mkdir -p $R
cat >$R/values.xml <<EOX
<values>
<value name="Serwer_Nazwa" type="string">127.0.0.1,${JK_DB_PORT:-3317}</value>
<value name="Serwer_Baza_Akronim" type="string">CDN_Firma</value>
<value name="Serwer_Uzytkownik" type="string">jk</value>
<value name="Serwer_Haslo" type="string">lkgrnz</value>
<value name="Nakladka_Operator" type="string">ADMIN</value>
<value name="Nakladka_Haslo" type="string">zwnrm</value>
<value name="Optima_Sciezka" type="string">$PWD/stubs/CDN</value>
<value name="Folder plików LOG eksportu" type="string">/tmp</value>
</values>
EOX
MONO_IOMAP=all LANG=pl_PL.UTF-8 exec mono out/JKImportRO3.exe
