# Builds the stand-in for Rug520.dll and the program, runs the test, starts the program.
STUB = stubs/libRug520.dll.so

test: build
	dotnet test tests

build: $(STUB)
	dotnet build src

$(STUB): stubs/Rug520.c stubs/Rug520.ld
	gcc -shared -fPIC -fuse-ld=gold -o $@ $^

run: build
	LD_LIBRARY_PATH=$(CURDIR)/stubs mono src/bin/Debug/net48/ConsoleApplication1.exe

.PHONY: test build run
