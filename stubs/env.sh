# Sourced by the start and test commands: the program's environment under Mono. It is made for
# sellers in India and reads its dates day first (en-IN); it reaches the internet stand-in as
# its proxy, and keeps its Windows-style paths.
export LANG=en_IN.UTF-8
export MONO_IOMAP=all
export http_proxy=http://127.0.0.1:3128 https_proxy=http://127.0.0.1:3128 no_proxy=127.0.0.1,localhost
