/*
 * Helpers shared by the payment terminal stand-ins (pay_*.c): the next trace number of the
 * terminal, the date and time of the call, fixed-width text fields and request field reading.
 */
#ifndef PAY_COMMON_H
#define PAY_COMMON_H

/* next 6-digit trace number (kept in $TMPDIR/printstubs_pay_trace), written as text to out[7] */
void pay_next_trace(char *out);
/* local date/time of the call formatted with strftime */
void pay_now(char *out, int size, const char *format);
/* masked number of the card the stand-in reads: "622200******" and the last four of trace */
void pay_card(char *out, const char *trace);
/* appends value to dst padded with spaces to width columns (a CJK character takes two), cut if longer */
void pay_put(char *dst, const char *value, int width);
/* copies len characters of src from pos into out (NUL-terminated), trimmed of spaces; "" if src is short */
void pay_take(char *out, const char *src, int pos, int len);
/* 1 when text is non-empty and all digits */
int pay_digits(const char *text);
/* value of the JSON string member "key" of a flat object, "" when absent or null */
void pay_json(char *out, int size, const char *json, const char *key);

#endif
