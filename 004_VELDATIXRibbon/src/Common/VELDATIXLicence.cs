namespace VELDATIX.Ribbon.Common
{
  /// <summary>
  /// Класс, определяющий лецензию на элемент
  /// </summary>
  public class VELDATIXLicence : System.ComponentModel.License
  {
    /// <summary>
    /// Конструктор
    /// </summary>
    public VELDATIXLicence()
    {
    }
    /// <summary>
    /// Переопределенный метод, освобождения ресурсов
    /// </summary>
    public override void Dispose()
    {
    }
    /// <summary>
    /// Переопределенное свойство, возвращает ключ лецензии
    /// </summary>
    public override string LicenseKey
    {
      // No license key is carried.
      get { return null; }
    }

  }
}
