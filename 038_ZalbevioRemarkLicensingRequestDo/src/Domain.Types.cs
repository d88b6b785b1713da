/*
 * Orders and hashes AuthenticationResult values case by case, reading each case's private fields
 * directly. The two compare methods switch on the left value's Tag, cast both arguments to that
 * case and compare its fields in a fixed order, returning 0 for any tag without a branch. They
 * differ only in which comparer handles the tuple and DateTime fields. The hash method seeds an
 * accumulator with the tag and folds each field in with a shift-and-add step around a fixed
 * constant, so the case number is mixed into every field-bearing result. Callers must pass two
 * values of the same case to the compare methods.
 */
namespace Zalbevio.Remark.Licensing.Request.Domain.Comparison {
  using Microsoft.FSharp.Core;
  using static Microsoft.FSharp.Core.ExtraTopLevelOperators;
  using System;
  using System.Collections;
  using System.Collections.Generic;

  /// <summary>
  /// Comparison and hashing helpers for authentication results.
  /// </summary>
  internal static class Types {

    /// <summary>
    /// Compares two authentication results of the same case using the generic comparer.
    /// </summary>
    internal static int CompareTo(Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult _this, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult obj, Unit unitVar0) {
      // Only the left value's tag picks the branch, and the right value is assumed to be the same
      // case. If it is not, the cast on the second argument throws InvalidCastException, and a
      // null _this throws on reading Tag.
      switch (_this.Tag) {
        case 0: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated authenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated authenticatedExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated)obj;

          bool exprKey_54 = authenticatedExpr._isActivationEnabled;
          bool exprKey_54_1 = authenticatedExpr_1._isActivationEnabled;
          // Booleans are ordered false before true by mapping them to 0 and 1. False against true
          // gives -1, true against false gives 1, and equal flags give 0.
          if ((exprKey_54 ? 1 : 0) < (exprKey_54_1 ? 1 : 0))
            return -1;
          else
            return (exprKey_54 ? 1 : 0) > (exprKey_54_1 ? 1 : 0) ? 1 : 0;
        }
        case 1: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials invalidCredentialsExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials invalidCredentialsExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials)obj;

          // This overload always uses the generic comparer, here and in the LicenseExpired branch.
          // CompareToWithComparer threads its caller's comparer into the same two calls instead.
          System.Collections.IComparer comp = LanguagePrimitives.GenericComparer;

          System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode> invalidCredentialsExprItem1 = invalidCredentialsExpr.item;
          System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode> invalidCredentialsExprItem1_1 = invalidCredentialsExpr_1.item;

          // The value tuple is compared item by item, serial number first, and the authentication
          // codes are compared only when the serial numbers tie.
          return LanguagePrimitives.HashCompare.GenericComparisonWithComparerIntrinsic<System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode>>(comp, invalidCredentialsExprItem1, invalidCredentialsExprItem1_1);
        }
        case 2: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired licenseExpiredExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired licenseExpiredExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired)obj;

          // Expiration date is the primary key, and the activation flag only breaks ties, so an
          // earlier date sorts first whatever its flag.
          int exprKey_53 = LanguagePrimitives.HashCompare.GenericComparisonWithComparerIntrinsic<System.DateTime>(LanguagePrimitives.GenericComparer, licenseExpiredExpr._expirationDate, licenseExpiredExpr_1._expirationDate);

          // Both non-zero outcomes pass the date comparison's own result through unchanged, so
          // callers should test its sign rather than expect exactly -1 or 1.
          if (exprKey_53 < 0)
            return exprKey_53;
          else if (exprKey_53 > 0)
            return exprKey_53;
          else {
            bool exprKey_54 = licenseExpiredExpr._isActivationEnabled;
            bool exprKey_54_1 = licenseExpiredExpr_1._isActivationEnabled;
            if ((exprKey_54 ? 1 : 0) < (exprKey_54_1 ? 1 : 0))
              return -1;
            else
              return (exprKey_54 ? 1 : 0) > (exprKey_54_1 ? 1 : 0) ? 1 : 0;
          }
        }
        case 4: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated licenseNotAuthenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated licenseNotAuthenticatedExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated)obj;

          string exprKey_55 = licenseNotAuthenticatedExpr._reason;
          string exprKey_55_1 = licenseNotAuthenticatedExpr_1._reason;
          // Ordinal comparison orders by UTF-16 code unit with no culture rules. A null reason
          // sorts before any non-null one, and two nulls compare equal.
          return string.CompareOrdinal(exprKey_55, exprKey_55_1);
        }
        // Any other tag, such as 3, returns 0, so two values of such a case always compare equal.
        default:
          return 0;
      }
    }

    /// <summary>
    /// Compares two authentication results of the same case using the given comparer.
    /// </summary>
    internal static int CompareToWithComparer(System.Collections.IComparer comp, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult _this, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult objTemp, Unit unitVar0) {
      // Mirrors CompareTo branch for branch. The comparer argument reaches only the tuple and
      // DateTime comparisons, while the booleans and the reason string are compared directly.
      switch (_this.Tag) {
        case 0: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated authenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated authenticatedExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated)objTemp;

          bool exprKey_54 = authenticatedExpr._isActivationEnabled;
          bool exprKey_54_1 = authenticatedExpr_1._isActivationEnabled;
          if ((exprKey_54 ? 1 : 0) < (exprKey_54_1 ? 1 : 0))
            return -1;
          else
            return (exprKey_54 ? 1 : 0) > (exprKey_54_1 ? 1 : 0) ? 1 : 0;
        }
        case 1: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials invalidCredentialsExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials invalidCredentialsExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials)objTemp;

          System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode> invalidCredentialsExprItem1 = invalidCredentialsExpr.item;
          System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode> invalidCredentialsExprItem1_1 = invalidCredentialsExpr_1.item;

          // comp is handed to the tuple comparison, so the caller's comparer governs how the
          // SerialNumber and AuthenticationCode items are ordered.
          return LanguagePrimitives.HashCompare.GenericComparisonWithComparerIntrinsic<System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode>>(comp, invalidCredentialsExprItem1, invalidCredentialsExprItem1_1);
        }
        case 2: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired licenseExpiredExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired licenseExpiredExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired)objTemp;

          // Same key order as CompareTo: the date decides first and the activation flag breaks
          // ties, but here the date comparison goes through comp.
          int exprKey_53 = LanguagePrimitives.HashCompare.GenericComparisonWithComparerIntrinsic<System.DateTime>(comp, licenseExpiredExpr._expirationDate, licenseExpiredExpr_1._expirationDate);

          if (exprKey_53 < 0)
            return exprKey_53;
          else if (exprKey_53 > 0)
            return exprKey_53;
          else {
            bool exprKey_54 = licenseExpiredExpr._isActivationEnabled;
            bool exprKey_54_1 = licenseExpiredExpr_1._isActivationEnabled;
            if ((exprKey_54 ? 1 : 0) < (exprKey_54_1 ? 1 : 0))
              return -1;
            else
              return (exprKey_54 ? 1 : 0) > (exprKey_54_1 ? 1 : 0) ? 1 : 0;
          }
        }
        case 4: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated licenseNotAuthenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated)_this;
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated licenseNotAuthenticatedExpr_1 = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated)objTemp;

          string exprKey_55 = licenseNotAuthenticatedExpr._reason;
          string exprKey_55_1 = licenseNotAuthenticatedExpr_1._reason;
          // Same ordinal rule as CompareTo; comp plays no part in ordering reasons.
          return string.CompareOrdinal(exprKey_55, exprKey_55_1);
        }
        default:
          return 0;
      }
    }

    /// <summary>
    /// Computes the hash code of an authentication result using the given equality comparer.
    /// </summary>
    internal static int GetHashCodeWithComparer(System.Collections.IEqualityComparer comp, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult _this, Unit unitVar0) {
      // num holds the running hash, and each branch first overwrites it with its tag number as the
      // seed.
      int num = 0;

      switch (_this.Tag) {
        case 0: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated authenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.Authenticated)_this;
          num = 0;
          // Every branch uses this combining step: add the field's hash to num shifted left 6 plus
          // num shifted right 2, then add the constant. With seed 0 the shifts contribute nothing,
          // so true yields -1640531527 + 1 = -1640531526 and false yields -1640531527.
          num = -1640531527 + ((authenticatedExpr._isActivationEnabled ? 1 : 0) + ((num << 6) + (num >> 2)));
          return num;
        }
        case 1: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials invalidCredentialsExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.InvalidCredentials)_this;
          num = 1;
          int num_1 = -1640531527;
          System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode> invalidCredentialsExprItem1 = invalidCredentialsExpr.item;

          // Seed 1 contributes (1 << 6) + (1 >> 2) = 64, so the result is the constant plus the
          // tuple's hash plus 64. comp is handed to the tuple hash.
          num = num_1 + (LanguagePrimitives.HashCompare.GenericHashWithComparerIntrinsic<System.ValueTuple<Zalbevio.Remark.Licensing.Request.Domain.SerialNumber, Zalbevio.Remark.Licensing.Request.Domain.AuthenticationCode>>(comp, invalidCredentialsExprItem1) + ((num << 6) + (num >> 2)));
          return num;
        }
        case 2: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired licenseExpiredExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseExpired)_this;
          num = 2;
          // Seed 2 contributes (2 << 6) + (2 >> 2) = 128, so a true flag gives -1640531527 + 129 =
          // -1640531398 before the date is folded in.
          num = -1640531527 + ((licenseExpiredExpr._isActivationEnabled ? 1 : 0) + ((num << 6) + (num >> 2)));
          // The flag is folded in before the date, which is the reverse of the comparison order.
          // The date hash goes through comp and is mixed with the previous num by the same shift
          // step.
          num = -1640531527 + (LanguagePrimitives.HashCompare.GenericHashWithComparerIntrinsic<System.DateTime>(comp, licenseExpiredExpr._expirationDate) + ((num << 6) + (num >> 2)));
          return num;
        }
        case 4: {
          Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated licenseNotAuthenticatedExpr = (Zalbevio.Remark.Licensing.Request.Domain.AuthenticationResult.LicenseNotAuthenticated)_this;
          num = 4;
          int num_2 = -1640531527;
          string licenseNotAuthenticatedExprReason = licenseNotAuthenticatedExpr._reason;
          int num_3;
          // A null reason hashes as 0. The string's own GetHashCode is used rather than comp, so a
          // custom equality comparer does not change this case's hash.
          if (licenseNotAuthenticatedExprReason != null)
            num_3 = ((object)licenseNotAuthenticatedExprReason).GetHashCode();
          else
            num_3 = 0;
          // Seed 4 contributes (4 << 6) + (4 >> 2) = 257, so a null reason hashes to -1640531527 +
          // 257 = -1640531270.
          num = num_2 + (num_3 + ((num << 6) + (num >> 2)));
          return num;
        }
        default:
          // Any other case hashes to its raw tag with no mixing; for example, a tag-3 value hashes
          // to 3.
          return _this._tag;
      }
    }
  }
}
