/*
 * Stand-in for the milk-checking unit, a device: plays the unit on a pseudo-terminal.
 *   milkunit PORT READINGS
 * links the path PORT (e.g. COM1, the program's default COM PORT) to the pseudo-terminal and
 * answers MilkChk's protocol (src/CComm.vb) until stopped. READINGS holds one stored reading a
 * line, as the 32 hex digits that the unit sends for it. Every line received and sent is printed.
 */
#define _DEFAULT_SOURCE
#define _XOPEN_SOURCE 600
#include <ctype.h>
#include <fcntl.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <unistd.h>

#define STX '\x02'
#define ETX '\x03'
#define ACK '\x06'
#define NAK '\x15'
#define READING_LEN 32
#define READINGS_PER_FRAME 4
#define MAX_READINGS 1000

static char readings[MAX_READINGS][READING_LEN + 1];
static int reading_count;
static const char *port_path;
static int master;

static void show(const char *dir, const char *line)
{
    printf("%s: ", dir);
    for (; *line; line++) {
        if (*line == STX) fputs("<STX>", stdout);
        else if (*line == ETX) fputs("<ETX>", stdout);
        else if (*line == ACK) fputs("<ACK>", stdout);
        else if (*line == NAK) fputs("<NAK>", stdout);
        else putchar(*line);
    }
    putchar('\n');
}

static void send_line(const char *line)
{
    char buf[512];
    int n = snprintf(buf, sizeof buf, "%s\r\n", line);
    show("SND", line);
    if (write(master, buf, (size_t)n) != n)
        perror("write");
}

static unsigned checksum(const char *from, const char *etx)
{
    unsigned sum = 0;
    for (; from <= etx; from++)
        sum += (unsigned char)*from;
    return sum & 0xFF;
}

/* STX, data, ETX and the checksum. */
static void send_frame(const char *data)
{
    char buf[512];
    int n = snprintf(buf, sizeof buf, "%c%s%c", STX, data, ETX);
    snprintf(buf + n, sizeof buf - (size_t)n, "%02X", checksum(buf, buf + n - 1));
    send_line(buf);
}

/* NAK, then the ASCII code of the error code in hex. */
static void send_nak(char code)
{
    char buf[8];
    snprintf(buf, sizeof buf, "%c%02X", NAK, (unsigned)code);
    send_line(buf);
}

/* Frame number frame of a transfer; past the readings, the empty frame that ends it. */
static void send_data(int frame)
{
    char data[READINGS_PER_FRAME * READING_LEN + 1] = "";
    int i;
    for (i = frame * READINGS_PER_FRAME;
         i < reading_count && i < (frame + 1) * READINGS_PER_FRAME; i++)
        strcat(data, readings[i]);
    send_frame(data);
}

static int hex_digits(const char *s, size_t n)
{
    size_t i;
    for (i = 0; i < n; i++)
        if (!isxdigit((unsigned char)s[i]))
            return 0;
    return 1;
}

static void set_clock(const char *data)
{
    unsigned f[6];
    int i;
    for (i = 0; i < 6; i++) {
        char pair[3] = { data[2 * i], data[2 * i + 1], '\0' };
        f[i] = (unsigned)strtoul(pair, NULL, 16);
    }
    printf("CLOCK: %04u/%02u/%02u %02u:%02u:%02u\n", 2000 + f[0], f[1], f[2], f[3], f[4], f[5]);
    send_line((char[]){ ACK, '\0' });
}

static int frame_no = -1;   /* the frame of a transfer last sent; -1 outside a transfer */

static void handle(const char *line)
{
    const char *etx;
    int frames = (reading_count + READINGS_PER_FRAME - 1) / READINGS_PER_FRAME;

    if (line[0] == ACK && frame_no >= 0) {
        if (frame_no < frames)
            send_data(++frame_no);
        else
            frame_no = -1;
        return;
    }
    if (line[0] == NAK && frame_no >= 0) {
        send_data(frame_no);
        return;
    }
    frame_no = -1;
    etx = strchr(line, ETX);
    if (line[0] != STX || etx == NULL || etx == line + 1) {
        send_nak('1');
        return;
    }
    if (strlen(etx + 1) != 2 || !hex_digits(etx + 1, 2)
        || strtoul(etx + 1, NULL, 16) != checksum(line, etx)) {
        send_nak('2');
        return;
    }
    if (line[1] == '1' && etx - line == 14 && hex_digits(line + 2, 12)) {
        set_clock(line + 2);
    } else if (line[1] == '2' && etx - line == 2) {
        frame_no = 0;
        send_data(frame_no);
    } else if (line[1] == '3' && etx - line == 2) {
        reading_count = 0;
        send_line((char[]){ ACK, '\0' });
    } else {
        send_nak('1');
    }
}

static void load_readings(const char *file)
{
    char buf[256];
    FILE *f = fopen(file, "r");
    if (f == NULL) {
        perror(file);
        exit(1);
    }
    while (reading_count < MAX_READINGS && fgets(buf, sizeof buf, f) != NULL) {
        buf[strcspn(buf, " \t\r\n")] = '\0';
        if (strlen(buf) == READING_LEN && hex_digits(buf, READING_LEN))
            strcpy(readings[reading_count++], buf);
    }
    fclose(f);
}

static void stop(int sig)
{
    (void)sig;
    unlink(port_path);
    _exit(0);
}

int main(int argc, char **argv)
{
    char line[512], c;
    size_t len = 0;
    struct termios tio;
    int slave;

    if (argc != 3) {
        fprintf(stderr, "usage: %s PORT READINGS\n", argv[0]);
        return 2;
    }
    setvbuf(stdout, NULL, _IOLBF, 0);
    load_readings(argv[2]);
    master = posix_openpt(O_RDWR | O_NOCTTY);
    if (master < 0 || grantpt(master) != 0 || unlockpt(master) != 0) {
        perror("posix_openpt");
        return 1;
    }
    /* Held open so that the port stays up while the program closes and opens it again. */
    slave = open(ptsname(master), O_RDWR | O_NOCTTY);
    tcgetattr(slave, &tio);
    cfmakeraw(&tio);
    tcsetattr(slave, TCSANOW, &tio);
    port_path = argv[1];
    unlink(port_path);
    if (symlink(ptsname(master), port_path) != 0) {
        perror(port_path);
        return 1;
    }
    signal(SIGINT, stop);
    signal(SIGTERM, stop);
    printf("%s -> %s, %d readings\n", port_path, ptsname(master), reading_count);

    while (read(master, &c, 1) == 1) {
        if (c == '\n') {
            if (len > 0 && line[len - 1] == '\r')
                len--;
            line[len] = '\0';
            show("RCV", line);
            if (len > 0)
                handle(line);
            len = 0;
        } else if (len < sizeof line - 1) {
            line[len++] = c;
        }
    }
    stop(0);
    return 0;
}
