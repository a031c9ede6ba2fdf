/*
 * Declares the static doubles Module1 shares, each zero until assigned, and cleanup methods whose
 * bodies do nothing.
 */
using System.Runtime.CompilerServices;

/// <summary>
/// The native side's static data that the Module1 initializers fill: each derived constant is 3, 5
/// or 7 times its base value, and each cleanup runs at unload for a static object.
/// </summary>
internal partial class Module1
{
    /// <summary>
    /// Like every field below, this is a plain static that holds 0.0 until Module1 code assigns it.
    /// None is readonly, so any later write changes the value for every reader.
    /// </summary>
    internal static double jtz;
    /// <summary>
    /// Names are declared ten to a line. A declaration line only groups names, so moving a name
    /// between lines or reordering them changes nothing.
    /// </summary>
    internal static double jtt, juf, jub, jtw, juc, jvf, juz, jvl, jvh, jvc;
    internal static double jvi, jwl, jwf, jwr, jwn, jwi, jwo, jxr, jxl, jxx;
    internal static double jxt, jxo, jxu, jyx, jyr, jzd, jyz, jyu, jza, kag;
    internal static double jzz, kam, kai, kad, kaj, kdo, kdi, kdu, kdq, kdl;
    internal static double kdr, keu, keo, kfb, kew, ker, kex, kgb, kfv, kgh;
    internal static double kgd, kfy, ldt, ldn, ldz, ldv, ldq, ldw, klf, klc;
    internal static double lfa, leu, lfg, lfc, lex, lfd, kmf, klz, kml, kmh;
    internal static double lgg, lga, lgm, lgi, lgd, lgj, lhm, lhg, kmc, lhs;
    internal static double lho, lhj, lhp, lis, lim, liy, liu, lip, liv, ljy;
    internal static double ljs, lke, lka, ljv, kmi, lkb, knl, knf, knr, knn;
    internal static double kni, kno, kor, kol, kox, kot, koo, kou, kpx, kpr;
    internal static double kqd, kpz, kpu, kqa, krd, kqx, krj, krf, kra, kge;
    internal static double krg, ksj, ksd, ksp, ksl, ksg, ksm, ktp, ktj, ktv;
    internal static double ktr, ktm, kts, khh, khb, kuv, kup, kvb, kux, kus;
    internal static double kuy, kwd, kvx, kwj, kwf, khn, khj, kwa, kwg, kxj;
    internal static double kxd, kxp, kxl, kxg, kxm, kyr, kyl, kyx, kyt, kyo;
    internal static double kyu, khe, khk, kin, kih, kit, kip, kik, kiq, kjt;
    internal static double kjn, kjz, kjv, kjq, kjw, kkz, kkt, klb, lab, kzv;
    internal static double lah, lad, kzy, lae, lbh, lbb, lbn, lbj, lbe, lbk;
    internal static double lcn, lch, lct, lcp, kkw, lck, lcq, lvg, lvm, lvo;
    internal static double lvs, lvj, lvp, lwm, lws, lwu, lwy, lwp, lwv, lxs;
    internal static double lxy, lya, lye, lxv, lyb, lyz, lzf, lzh, lzl, lzc;
    internal static double lzi, mao, mav, max, mbb, mar, may, mbv, mcb, mcd;
    internal static double mch, mby, mce, mdb, mdh, mdj, mdn, mde, mdk, mej;
    internal static double mep, mer, mev, mem, mes, mft, mga, mgc, mgg, mfx;
    internal static double mgd, mhg, mhm, mho, mhs, mhj, mhp, mio, miu, miw;
    internal static double mja, mir, mix, mjy, mke, mkg, mkk, mkb, mkh, mle;
    internal static double mlk, mlm, mlq, lky, lle, llg, llk, llb, llh, lme;
    internal static double lmk, lmm, lmq, lmh, lmn, lnk, lnq, lns, lnw, lnn;
    internal static double lnt, lpc, lpi, lpk, lpo, lpf, lpl, lqi, lqo, lqq;
    internal static double lqu, lql, lqr, lro, lru, lrw, lsa, lrr, lrx, lsu;
    internal static double lta, ltc, ltg, lsx, ltd, lua, lug, lui, lum, lud;
    internal static double luj, moc, moi, mok, moo, mof, mlh, mol, mln, mmm;
    internal static double mms, mpi, mpo, mpq, mpu, mpl, mpr, mmu, mmy, mmp;
    internal static double mmv, mqo, mqu, mqw, mra, mqr, mqx, mru, msa, msc;
    internal static double msh, mrx, msd, mtd, mtk, mtm, mtq, mth, mtn, nhm;
    internal static double nhg, nhs, nho, nhj, nhp, nis, nim, niy, niu, nip;
    internal static double niv, nka, nju, nkg, nkc, njx, nkd, muz, mut, mvf;
    internal static double mvb, muw, mvc, mwf, mvz, mwl, mwh, mwc, mwi, mxl;
    internal static double mxf, mxr, mxn, mxi, mxo, myr, myl, myx, myt, myo;
    internal static double myu, mzx, mzr, nad, mzz, mzu, naa, nbd, nax, nbj;
    internal static double nbf, nba, nbg, ncj, ncd, ncp, ncl, ncg, ncm, ndp;
    internal static double ndj, ndv, ndr, ndm, nds, nez, ner, nff, nfb, nev;
    /// <summary>
    /// Each Times field is a separate static, not computed from its base when read. A later write
    /// to s_baseB1 leaves s_baseB1Times3, Times5 and Times7 at their old values until they are
    /// assigned again.
    /// </summary>
    internal static double nfc, s_baseA1, s_baseA1Times3, s_baseB1, s_baseB1Times3, s_baseB1Times5, s_baseB1Times7, s_baseA2, s_baseA2Times3, s_baseB2;
    /// <summary>
    /// Each A base has only a Times3 partner, while each B base has Times3, Times5 and Times7; the
    /// third pair of bases closes the list.
    /// </summary>
    internal static double s_baseB2Times3, s_baseB2Times5, s_baseB2Times7, s_baseA3, s_baseA3Times3, s_baseB3, s_baseB3Times3, s_baseB3Times5, s_baseB3Times7;

    // The static objects these cleanups belong to hold no native resources here, so nothing is
    // left to release when they run.
    internal static void CleanupA() { }
    /// <summary>
    /// Every cleanup has an empty body, so calling one twice, out of order or not at all leaves
    /// Module1's state unchanged.
    /// </summary>
    internal static void CleanupB() { }
    internal static void CleanupC() { }
    /// <summary>
    /// The numbered cleanups are separate methods with identical empty bodies. Each is its own
    /// name, so removing one breaks any code that refers to it even though it does nothing.
    /// </summary>
    internal static void StaticObjectCleanup01() { }
    internal static void StaticObjectCleanup02() { }
    internal static void StaticObjectCleanup03() { }
    internal static void StaticObjectCleanup04() { }
    internal static void StaticObjectCleanup05() { }
    internal static void StaticObjectCleanup06() { }
    internal static void StaticObjectCleanup07() { }
    internal static void StaticObjectCleanup08() { }
    internal static void StaticObjectCleanup09() { }
    internal static void StaticObjectCleanup10() { }
    internal static void StaticObjectCleanup11() { }
    internal static void StaticObjectCleanup12() { }
    internal static void StaticObjectCleanup13() { }
    internal static void StaticObjectCleanup14() { }
    internal static void StaticObjectCleanup15() { }
    internal static void StaticObjectCleanup16() { }
    internal static void StaticObjectCleanup17() { }
    internal static void StaticObjectCleanup18() { }
    internal static void StaticObjectCleanup19() { }
    internal static void StaticObjectCleanup20() { }
    internal static void StaticObjectCleanup21() { }
    internal static void StaticObjectCleanup22() { }
    internal static void StaticObjectCleanup23() { }
    internal static void StaticObjectCleanup24() { }
    internal static void StaticObjectCleanup25() { }
    internal static void StaticObjectCleanup26() { }
    internal static void StaticObjectCleanup27() { }
    internal static void StaticObjectCleanup28() { }
    internal static void StaticObjectCleanup29() { }
    internal static void StaticObjectCleanup30() { }
    internal static void StaticObjectCleanup31() { }
    internal static void StaticObjectCleanup32() { }
    internal static void StaticObjectCleanup33() { }
    internal static void StaticObjectCleanup34() { }
    internal static void StaticObjectCleanup35() { }
    internal static void StaticObjectCleanup36() { }
    internal static void StaticObjectCleanup37() { }
    internal static void StaticObjectCleanup38() { }
    internal static void StaticObjectCleanup39() { }
}
