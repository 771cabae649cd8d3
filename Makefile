# Builds FoldCheckEvt (with NonZip and the stand-ins in stubs/) and runs the tests under Xvfb.
BIN = FoldCheckEvt/bin/Debug/net48
TESTBIN = tests/FoldCheckEvt.Tests/bin/Debug/net48

build: stubs/wininet/libwininet.so
	dotnet build FoldCheckEvt/FoldCheckEvt.vbproj
	dotnet build stubs/RegisterTxt/RegisterTxt.vbproj

stubs/wininet/libwininet.so: stubs/wininet/wininet.c
	gcc -Wall -shared -fPIC -o $@ $< -lcurl

test: stubs/wininet/libwininet.so
	dotnet build tests/FoldCheckEvt.Tests/FoldCheckEvt.Tests.vbproj
	cd $(TESTBIN) && xvfb-run -a -s "-screen 0 1024x768x24" env MONO_IOMAP=all mono FoldCheckEvt.Tests.exe

# Starts FoldCheckEvt under Xvfb display :99 with a window manager (openbox) and a system tray
# (trayer) in it, the stand-ins of stubs/bin on PATH and the stand-in editor registered for .txt.
start: build
	mono stubs/RegisterTxt/bin/Debug/net48/RegisterTxt.exe $(CURDIR)/stubs/bin/texteditor
	(Xvfb :99 -screen 0 1280x1024x24 &) ; sleep 1
	(DISPLAY=:99 openbox &) ; sleep 1
	(DISPLAY=:99 trayer --edge top --align right --widthtype pixel --width 200 --height 24 &) ; sleep 1
	cd $(BIN) && PATH=$(CURDIR)/stubs/bin:$$PATH DISPLAY=:99 MONO_IOMAP=all mono FoldCheckEvt.exe

.PHONY: build test start
