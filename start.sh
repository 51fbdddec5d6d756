#!/usr/bin/env bash
# Starts the program with its stand-ins: the site stand-in (stubs/site) on 127.0.0.1, reached through
# http_proxy, and the stand-in renderer for the WebBrowser control (stubs/mono-webkit).
# Settings (environment): SITE_PORT (8642), SITE_ACCOUNTS (accounts file), SITE_NEWEST (newest version
# the update page offers, 310), SITE_DOWNLOAD (the file download.php sends, the built program).
# Run `dotnet build zalmenia.sln` first. Without a display it runs under xvfb-run.
set -eu
cd "$(dirname "$0")"
out=bin/Debug/net48
port=${SITE_PORT:-8642}
mkdir -p "${XDG_DATA_HOME:-$HOME/.local/share}/zalmenia-site"
mono stubs/site/$out/site.exe "$port" "${SITE_ACCOUNTS:-${XDG_DATA_HOME:-$HOME/.local/share}/zalmenia-site/accounts.txt}" \
  "${SITE_NEWEST:-310}" "${SITE_DOWNLOAD:-$PWD/src/$out/zalmenia.exe}" &
site=$!
trap 'kill $site 2>/dev/null' EXIT
sleep 1
run() { http_proxy=http://127.0.0.1:$port MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit MONO_PATH=$PWD/stubs/mono-webkit/$out mono src/$out/zalmenia.exe; }
if [ -n "${DISPLAY:-}" ]; then run; else export -f run; export port out; xvfb-run -a -s "-screen 0 1024x768x24" bash -c run; fi
