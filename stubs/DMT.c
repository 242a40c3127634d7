/* Stand-in for DMT.dll, a Windows DLL not to be had here: the calls of src/DMT.vb on libmodbus. */
#include <modbus/modbus.h>
#include <arpa/inet.h>
#include <errno.h>
#include <poll.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

static modbus_t *conn[256];
static short mode[256]; /* 0 TCP, 1 ASCII, 2 RTU: also the bytes after the data */
static int err[2]; /* serial, socket */

static short fail(short n)
{
	err[!mode[n]] = errno;
	return -1;
}

static short open_conn(short n, short m, modbus_t *ctx)
{
	conn[n] = ctx;
	mode[n] = m;
	return ctx && modbus_connect(ctx) == 0 ? 1 : fail(n);
}

short OpenModbusSerial(short n, int baud, short len, char parity, short stop, short m)
{
	char dev[24];
	sprintf(dev, "/dev/ttyS%d", n - 1);
	return open_conn(n, m, modbus_new_rtu(dev, baud, parity, len, stop));
}

short OpenModbusTCPSocket(short n, unsigned ip)
{
	return open_conn(n, 0, modbus_new_tcp(inet_ntoa((struct in_addr){ip}), 502));
}

void CloseSerial(short n)
{
	modbus_close(conn[n]);
	modbus_free(conn[n]);
	conn[n] = NULL;
}

void CloseSocket(short n) { CloseSerial(n); }

short RequestData(short type, short n, short station, short func, unsigned char *tx, short len)
{
	uint8_t req[260] = {station, func};
	char frame[530] = ":";
	int rc, lrc = 0;
	memcpy(req + 2, tx, len);
	modbus_set_slave(conn[n], station);
	if (mode[n] == 1) {
		for (int i = 0; i < len + 2; lrc -= req[i++])
			sprintf(frame + 1 + 2 * i, "%02X", req[i]);
		rc = dprintf(modbus_get_socket(conn[n]), "%s%02X\r\n", frame, lrc & 255);
	} else
		rc = modbus_send_raw_request(conn[n], req, len + 2);
	return rc < 0 ? fail(n) : rc;
}

short ReadSelect(short n, short ms)
{
	struct pollfd p = {modbus_get_socket(conn[n]), POLLIN};
	int rc = poll(&p, 1, ms);
	return rc < 0 ? fail(n) : rc;
}

short ResponseData(short type, short n, short *station, short *func, unsigned char *rx)
{
	uint8_t rsp[260];
	char line[520];
	int rc, k = 0, h = modbus_get_header_length(conn[n]), t = mode[n];
	if (t == 1) {
		while (k < 520 && read(modbus_get_socket(conn[n]), line + k, 1) == 1 && line[k++] != '\n');
		rc = (k - 3) / 2;
		for (int i = 0; i < rc; i++) sscanf(line + 1 + 2 * i, "%2hhx", rsp + i);
	} else
		rc = modbus_receive_confirmation(conn[n], rsp);
	if (rc < h + 1 + t) return fail(n);
	*station = rsp[h - 1];
	*func = rsp[h];
	memcpy(rx, rsp + h + 1, rc -= h + 1 + t);
	return rc;
}

int GetLastSerialErr(void) { return err[0]; }
int GetLastSocketErr(void) { return err[1]; }
void ResetSerialErr(void) { err[0] = 0; }
void ResetSocketErr(void) { err[1] = 0; }
