#TARGET_NAME="Html5 Game"
