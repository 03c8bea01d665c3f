#!/bin/bash
# Starts the program here on the stand-ins: loads the stand-in databases anew (stubs/bazy.sh),
# writes the settings that point the program at them into Mono's registry (keeping the others),
# and runs it under Xvfb. OPTIMA_STANDIN is the ERP API stand-in's own setting.
set -e
cd "$(dirname "$0")/.."
bash stubs/bazy.sh
dotnet build -v q -nologo src >/dev/null
python3 - "$PWD/stubs" <<'P'
import os, sys, xml.etree.ElementTree as ET
d = os.path.expanduser('~/.mono/registry/CurrentUser/software/jk_bibliotekax_3_5')
os.makedirs(d, exist_ok=True)
f = os.path.join(d, 'values.xml')
root = ET.parse(f).getroot() if os.path.exists(f) else ET.Element('values')
shop = 'localhost;sklep;sklep;sklep'
for name, value in {'Serwer_Provider': 'Npgsql', 'Serwer_Nazwa': 'localhost', 'Serwer_Uzytkownik': 'postgres',
        'Serwer_Haslo': '', 'Serwer_Baza_Akronim': 'CDN_Firma', 'Serwer_Baza_Konfiguracja': 'CDN_Firma2',
        'Sciezka_Optima': sys.argv[1], 'Nakladka_Operator': 'ADMIN', 'Nakladka_Haslo': '',
        'Sklep01': shop, 'Sklep_FZ01': shop, 'Stany Magazynowe': shop}.items():
    for v in root.findall('value'):
        if v.get('name') == name: root.remove(v)
    ET.SubElement(root, 'value', name=name, type='string').text = value
ET.ElementTree(root).write(f, encoding='utf-8')
P
export OPTIMA_STANDIN="Host=localhost;Username=postgres;Database=CDN_Firma" MONO_IOMAP=all
exec xvfb-run -a -s "-screen 0 1024x768x24" mono src/bin/Debug/net48/JKPresta2OPT.exe
