# `make test` builds the stand-in camera, the program and its tests, and runs the tests under
# Xvfb; `make run` starts the program with the stand-in camera on the frames of stubs/frames.
XUNIT = $(or $(NUGET_PACKAGES),$(HOME)/.nuget/packages)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
CAMERA ?= stubs/frames
export LD_LIBRARY_PATH := $(CURDIR)/stubs

build:
	gcc -shared -fPIC -Wall $$(pkg-config --cflags mono-2) -o stubs/libavicap32.so stubs/avicap32.c
	ln -sf libavicap32.so stubs/libuser32.so
	dotnet build src
	dotnet build tests

test: build
	timeout 900 xvfb-run -a mono $(XUNIT) tests/bin/Debug/net48/Pixeldance.Tests.exe

run: build
	PIXELDANCE_CAMERA=$(CAMERA) mono src/bin/Debug/net48/Pixeldance.exe

.PHONY: build test run
