# Sourced by start.sh and test.sh: what ZenbeLor needs around it on this machine. An X display
# (Xvfb when there is none), CUPS listing a printer queue (Mono's InstalledPrinters asks CUPS),
# MONO_IOMAP=all for the code's backslash paths, and stubs/ first on PATH for msiexec.
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :77 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:77
  sleep 1
fi
if ! lpstat -e 2>/dev/null | grep -q .; then
  pgrep -x cupsd >/dev/null || cupsd
  for _ in 1 2 3 4 5 6 7 8 9 10; do
    lpadmin -p ZENBELOR -E -v file:///dev/null 2>/dev/null && break
    sleep 1
  done
fi
