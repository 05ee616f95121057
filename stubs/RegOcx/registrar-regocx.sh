#!/usr/bin/env bash
# Stand-in for the RegOcx installer (a Windows host program): writes the uninstall entry
# "RegOcx versão 2.0" that ValidaRegOcx looks for (HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\
# Uninstall) into Mono's registry, which is a folder of files (/etc/mono/registry; needs root).
set -euo pipefail
chave="/etc/mono/registry/LocalMachine/software/microsoft/windows/currentversion/uninstall/regocx"
mkdir -p "$chave"
cat > "$chave/values.xml" <<'XML'
<values>
<value name="DisplayName"
type="string">RegOcx versão 2.0</value>
</values>
XML
echo "RegOcx versão 2.0 registrado em $chave"
