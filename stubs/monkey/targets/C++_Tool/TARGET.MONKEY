#TARGET_NAME="C++ Tool"
