/* Stand-in for DivSufSort64.dll, the native Windows library that src/DivSufSort.vb imports: it
   exports divbwt and divunbwt with the signatures declared there and hands the work on to
   Debian's libdivsufsort (package libdivsufsort-dev). src/FBC.vbproj builds it. */
#include <stdlib.h>
#include <divsufsort.h>

/* This export takes the name of the library's own divbwt, so the forward transform is asked of
   divsufsort and bw_transform, which give the same output and primary index. */
saidx_t divbwt(const sauchar_t *T, sauchar_t *U, saidx_t *A, saidx_t n) {
  saidx_t idx;
  saidx_t *SA = A != NULL ? A : malloc(sizeof(saidx_t) * (n > 0 ? n : 1));
  if (SA == NULL) return -2;
  if (divsufsort(T, SA, n) != 0 || bw_transform(T, U, SA, n, &idx) != 0) idx = -2;
  if (A == NULL) free(SA);
  return idx;
}

saint_t divunbwt(const sauchar_t *T, sauchar_t *U, saidx_t *A, saidx_t n, saidx_t idx) {
  return inverse_bw_transform(T, U, A, n, idx);
}
