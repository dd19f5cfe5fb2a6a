#!/bin/sh
# Stand-in update server: builds DIR (update_inf.xml, stand-in installer KsSetup.exe, KsSetup.exe.html) for
#   python3 -m http.server PORT --bind 127.0.0.1 --directory DIR
# Usage: make.sh DIR [PORT=8765] [PAD_KB=0 (zero bytes appended to the installer, for a slower download)]
set -e
D=$1; P=${2:-8765}; PAD=${3:-0}
mkdir -p "$D"
mcs -out:"$D/KsSetup.exe" "$(dirname "$0")/../installer/KsSetup.cs"
head -c $((PAD * 1024)) /dev/zero >> "$D/KsSetup.exe"
KB=$((($(stat -c %s "$D/KsSetup.exe") + 1023) / 1024))
cat > "$D/update_inf.xml" <<X
<?xml version="1.0" encoding="utf-8"?>
<root>
  <update_inf><flg></flg><version>1.0.0.0</version><url>http://127.0.0.1:$P/KsOld.exe</url><size>1</size></update_inf>
  <update_inf><flg>*</flg><version>2.0.0.0</version><url>http://127.0.0.1:$P/KsSetup.exe</url><size>$KB</size></update_inf>
</root>
X
echo '<html><body>KsSetup update</body></html>' > "$D/KsSetup.exe.html"
