/* Stand-in for DSLVVb.dll, the password library the add-in declares (built as libDSLVVb.so).
   Encrypt turns a password into printable hex text with a keyed XOR, Decrypt turns that text back.
   Each writes its result into the caller's buffer, ended by '\0', and returns nonzero on success. */
#include <stdio.h>
#include <string.h>

static const char KEY[] = "ELDALIO stand-in key";

static unsigned char mask(size_t i)
{
    return (unsigned char)(KEY[i % (sizeof KEY - 1)] + 31 * i);
}

int Encrypt(const char *password, char *encrypted)
{
    if (password == NULL || encrypted == NULL)
        return 0;
    size_t n = strlen(password);
    for (size_t i = 0; i < n; i++)
        sprintf(encrypted + 2 * i, "%02X", (unsigned char)password[i] ^ mask(i));
    encrypted[2 * n] = '\0';
    return 1;
}

int Decrypt(const char *encrypted, char *password)
{
    if (encrypted == NULL || password == NULL)
        return 0;
    size_t n = strlen(encrypted);
    if (n % 2 != 0 || strspn(encrypted, "0123456789ABCDEFabcdef") != n)
        return 0;
    for (size_t i = 0; i < n / 2; i++) {
        unsigned int value;
        sscanf(encrypted + 2 * i, "%2X", &value);
        password[i] = (char)(value ^ mask(i));
    }
    password[n / 2] = '\0';
    return 1;
}
