#!/usr/bin/env bash
# Installs what a fresh machine lacks to build and run the code base: Mono (runs the net48 assemblies), Xvfb (a display for WinForms), libgdiplus,
# and the Hunspell dictionaries that part 004 embeds.
set -euo pipefail
if ! dpkg -s mono-complete xvfb libgdiplus xauth hunspell-pt-pt hunspell-pt-br hunspell-ca hunspell-en-gb hunspell-en-us hunspell-es >/dev/null 2>&1; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb libgdiplus xauth \
    hunspell-pt-pt hunspell-pt-br hunspell-ca hunspell-en-gb hunspell-en-us hunspell-es
fi
