#!/usr/bin/env bash
# Registers this folder as the simulator install in Mono's registry (current user), under the key
# and value that the program reads: ...\Microsoft Games\flight simulator\9.0, "EXE Path".
here=$(cd "$(dirname "$0")" && pwd)
key="$HOME/.mono/registry/CurrentUser/software/microsoft/microsoft games/flight simulator/9.0"
mkdir -p "$key"
cat > "$key/values.xml" <<XML
<values>
<value name="EXE Path" type="string">$here</value>
</values>
XML
echo "registered $here"
