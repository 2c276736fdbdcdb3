// TiltEffect's pixel shader, ps_2_0 assembly (WPF's software renderer runs only ps_2_0).
// The picture is a flat card tilted in space: the projective map of the unit square that takes
// (0,0) to Pt1, (1,0) to Pt2, (0,1) to Pt3 and (1,1) to Pt4 is
//     p = (Pt1 + A u + B v) / (1 + g u + h v)
// and each output pixel p solves (A - p g) u + (B - p h) v = p - Pt1 for the card coordinate
// (u, v) by Cramer's rule, then samples the picture there. Outside the card it is transparent.
// t0 is the texture coordinate, s0 the Input sampler, c0..c3 hold Pt1..Pt4 in .xy; WPF fills the
// rest of those registers, so only .xy is read. An instruction may read just one c register,
// hence the copies into r0..r3 first.
ps_2_0
def c4, 0, 1, 0, 0
dcl t0.xy
dcl_2d s0

mov r0.xy, c0                   // Pt1
mov r1.xy, c1                   // Pt2
mov r2.xy, c2                   // Pt3
mov r3.xy, c3                   // Pt4

// S = Pt1 - Pt2 + Pt4 - Pt3 is zero for a parallelogram, which leaves g = h = 0 (affine).
sub r4.xy, r0, r1
add r4.xy, r4, r3
sub r4.xy, r4, r2
sub r5.xy, r1, r3               // d1 = Pt2 - Pt4
sub r6.xy, r2, r3               // d2 = Pt3 - Pt4

// g = det(S, d2) / det(d1, d2), h = det(d1, S) / det(d1, d2)
mul r7.x, r5.x, r6.y
mad r7.x, -r5.y, r6.x, r7.x     // det(d1, d2)
mul r7.y, r4.x, r6.y
mad r7.y, -r4.y, r6.x, r7.y     // det(S, d2)
mul r7.z, r5.x, r4.y
mad r7.z, -r5.y, r4.x, r7.z     // det(d1, S)
rcp r7.w, r7.x
mul r7.yz, r7, r7.w             // g in .y, h in .z

// A = Pt2 (1 + g) - Pt1, B = Pt3 (1 + h) - Pt1
mad r5.xy, r1, r7.y, r1
sub r5.xy, r5, r0
mad r6.xy, r2, r7.z, r2
sub r6.xy, r6, r0

// The columns A - p g and B - p h, and the right-hand side p - Pt1.
mad r8.xy, -t0, r7.y, r5
mad r9.xy, -t0, r7.z, r6
sub r10.xy, t0, r0

// u = det(p - Pt1, B - p h) / det, v = det(A - p g, p - Pt1) / det
mul r11.x, r8.x, r9.y
mad r11.x, -r8.y, r9.x, r11.x
rcp r11.x, r11.x
mul r1.x, r10.x, r9.y
mad r1.x, -r10.y, r9.x, r1.x
mul r1.y, r8.x, r10.y
mad r1.y, -r8.y, r10.x, r1.y
mul r1.xy, r1, r11.x            // (u, v)
add r2.xy, -r1, c4.y            // (1 - u, 1 - v)

// Keep the sample only where u, v, 1 - u and 1 - v are all >= 0. cmp takes the last operand
// for a NaN too, so corners that meet (a zero determinant) leave the pixel transparent.
texld r3, r1, s0
cmp r3, r1.x, r3, c4.x
cmp r3, r1.y, r3, c4.x
cmp r3, r2.x, r3, c4.x
cmp r3, r2.y, r3, c4.x
mov oC0, r3
